' Turns three kinds of VAV resources (differential pressure, actuator position and actuator
' command) into ordered JSON configuration requests. Each Gfx writer builds the same sequence: an
' IO module request, a hardware IO request, a BACnet request, and then the BacnetHardwareIO
' binding request. Each request carries a delegate that registers, for the resource's runtime
' type, the writer that serializes it in that step. Hardware IO and BACnet writers name an
' attribute provider and a context constant through ObjectAttributeProvider, and the provider uses
' that context to rename or hide properties. In this way one resource yields a hardware IO shape
' in one request and a BACnet shape in another, and the hardware IO writers also add a module
' number, a hardware key and a fixed 0–10 V linear input configuration.
Imports Braretix.Gpl.Model.Configuration.IP.Synchronization
Imports Braretix.Shared
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Resources
Imports System.ComponentModel
Imports Newtonsoft.Json.Linq


Namespace Configuration.IP2.Synchronization

#Region "IP2VavDiffPressureResource"

    ''' <summary>
    ''' Provides the JsonAttribute of the object passed into the GetPropertiesAttributes() method
    ''' </summary>
    Public Class IP2VavDiffPressureResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        ''' <summary>
        ''' The writer classes pass these constants to their ObjectAttributeProvider attributes
        ''' instead of literals, so the values stay in step with the Select Case in
        ''' GetPropertiesAttributes.
        ''' </summary>
        Public Const HardwareIOContext As String = "HardwareIO"
        Public Const BacnetContext As String = "Bacnet"

        ''' <summary>
        ''' This is set only by the constructor and selects the property mapping in
        ''' GetPropertiesAttributes. A value other than the two constants adds only the base
        ''' attributes and the units name.
        ''' </summary>
        Public ReadOnly Property ProviderContext As String

        ''' <summary>
        ''' Used when no context is given. The value passed matches neither constant, so only the
        ''' context-independent attributes are added.
        ''' </summary>
        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(providerContext As String)
            _ProviderContext = providerContext
        End Sub

        ''' <summary>
        ''' IsAssignableFrom also accepts subclasses, so derived resource types are handled by this
        ''' provider too.
        ''' </summary>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The order is fixed: base provider attributes first, then the units name that applies in
        ''' every context, then the mapping for at most one context.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' TryCast yields Nothing for any other container type, and then only the base
            ' attributes are added and nothing here throws.
            Dim diffpressureResource As IP2VavDiffPressureResource = TryCast(container, IP2VavDiffPressureResource)

            If diffpressureResource IsNot Nothing Then
                ' ObjectUnit is named units in both contexts, so it is added once before the
                ' context switch instead of in each branch.
                propertyAttributes.AddAttribute(diffpressureResource.ObjectUnit, New JsonPropertyNameAttribute("units"))

                Select Case ProviderContext

                    Case HardwareIOContext
                        GetHardwareIOPropertiesAttributes(diffpressureResource, propertyAttributes)

                    Case BacnetContext
                        GetBacnetPropertiesAttributes(diffpressureResource, propertyAttributes)

                    Case Else
                        ' An unknown context adds no mapping beyond the base attributes and units,
                        ' and leaves the rest of the properties as the base provider set them.
                        Return

                End Select

            End If
        End Sub

        ''' <summary>
        ''' Hardware IO payload: the broadcast, COV and alarm properties are hidden with
        ''' JsonVisibleAttribute(False), and ObjectName is emitted as name instead of object-name.
        ''' </summary>
        Private Sub GetHardwareIOPropertiesAttributes(resource As IP2VavDiffPressureResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <summary>
        ''' BACnet payload: the same properties stay visible under hyphenated names. CovPeriod is
        ''' emitted as cov-max-send-time, not as a period key, so consumers of this JSON find it
        ''' under that name.
        ''' </summary>
        Private Sub GetBacnetPropertiesAttributes(resource As IP2VavDiffPressureResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("object-name"))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))
        End Sub
    End Class


    ''' <summary>
    ''' The attribute names the provider type together with HardwareIOContext. The provider switches
    ''' on this value, which selects the hardware IO mapping: COV, broadcast and alarm hidden, and
    ''' ObjectName written as name.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavDiffPressureResourceJsonAttributeProvider), IP2VavDiffPressureResourceJsonAttributeProvider.HardwareIOContext)>
    Public Class IP2VavDiffPressureResourceHardwareIOJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' A typed view over the base ObjectToWrite. Getter and setter share the single base value,
        ''' and the CType in the getter throws InvalidCastException if the base holds a different
        ''' type.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2VavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavDiffPressureResource)
            End Get
            Set(value As IP2VavDiffPressureResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts the resource type and its subclasses, matching the types the provider's
        ''' CanProvide accepts.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base virtual properties are written first, and then the module number and the
        ''' constant input configuration are added to the same root node.
        ''' </summary>
        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteModuleNumberToJObject(rootNode)
            WriteInputConfigToJObject(rootNode)
        End Sub

        ''' <summary>
        ''' Replaces the base key with the resource's hardware id, so this entry is keyed by
        ''' hardware identity and not by whatever the base writer uses.
        ''' </summary>
        Protected Overrides Sub WriteKeyToJObject(rootNode As JContainer)

            Json.JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetHardwareId)
        End Sub

        ''' <summary>
        ''' The empty override keeps the base writer's object identifier out of the hardware IO
        ''' payload.
        ''' </summary>
        Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As JContainer)
            'do nothing
        End Sub

        Private Sub WriteModuleNumberToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' The module number is written as a string through ToString, not as a JSON number.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "module", ObjectToWrite.GetModuleNumber.ToString())
        End Sub

        ''' <summary>
        ''' Writes a constant analog input configuration. No value here is read from the resource,
        ''' so every diff-pressure resource gets the same settings.
        ''' </summary>
        Private Sub WriteInputConfigToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)

            ' The two points map signal x to value y: (0,0) and (10,100). On the line between
            ' them, a signal of 5 gives 50. The endpoints match signal-low-limit and
            ' signal-high-limit (0 and 10) and minimum and maximum (0 and 100) written below.
            Dim lookuptable As JArray = New JArray
            lookuptable.Add(
                        New JObject(
                        New JProperty("x", 0.0),
                        New JProperty("y", 0.0)
                        )
                    )

            lookuptable.Add(
                        New JObject(
                        New JProperty("x", 10.0),
                        New JProperty("y", 100.0)
                        )
                    )

            'So here we are writing an array into a given property
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-interpretation", "Linear")
            ' Voltage0To10Volts agrees with the upper x of 10 in the table and with
            ' signal-high-limit. Changing the voltage range means changing all three together.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-type", "Voltage0To10Volts")
            Json.JsonTools.WriteElementValueFromPath(rootNode, "default-value", 0.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "lookup-table", lookuptable)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "maximum", 100.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "minimum", 0.0)
            ' The slash-separated paths group these flags under an options node. Each flag is
            ' written as False, which turns off reversing, filtering, overriding and the range and
            ' fault checks.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/reverse-action", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/use-filter", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/use-override", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/check-out-of-range", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/check-signal-fault", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/smooth-curve", False)
            ' Both offsets are zero, so the table mapping is applied without any shift.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-offset", 0.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-low-limit", 0.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-high-limit", 10.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "offset", 0.0)

        End Sub

    End Class

    ''' <summary>
    ''' Pairs this writer with the provider's BacnetContext, which gives BACnet names such as
    ''' object-name, cov-increment and cov-max-send-time.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavDiffPressureResourceJsonAttributeProvider), IP2VavDiffPressureResourceJsonAttributeProvider.BacnetContext)>
    Public Class IP2VavDiffPressureResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        Public Shadows Property ObjectToWrite As IP2VavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavDiffPressureResource)
            End Get
            Set(value As IP2VavDiffPressureResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Only the CovIncrement property is intercepted, compared by reference with Is. Its Single
        ''' value is written directly at cov-increment, and the method returns before the base
        ''' writer sees it. Every other property goes through the base writer unchanged.
        ''' </summary>
        Protected Overrides Sub WritePropertyToJObject(prop As ObjectProperty, node As JContainer)

            If prop Is ObjectToWrite.CovIncrement Then
                ' The CType throws InvalidCastException if CovIncrement is not a
                ' GenericProperty(Of Single).
                Dim covIncrValue As Single = CType(ObjectToWrite.CovIncrement, GenericProperty(Of Single)).Value
                Json.JsonTools.WriteElementValueFromPath(node, "cov-increment", covIncrValue)
                Return
            End If

            MyBase.WritePropertyToJObject(prop, node)
        End Sub
    End Class

    ''' <summary>
    ''' Top-level writer that does not serialize the resource's properties itself. It assembles the
    ''' configuration requests, and each request chooses its own writer for the resource.
    ''' </summary>
    Public Class IP2VavDiffPressureResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Shadows Property ObjectToWrite As IP2VavDiffPressureResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavDiffPressureResource)
            End Get
            Set(value As IP2VavDiffPressureResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavDiffPressureResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The three fixed requests are built first in the order shown, and only then are the
        ''' binding requests appended.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            'packaging order is critical, hence the use of collection initializer
            Dim requests As New List(Of IP2ConfigurationRequest) From {
                GetHardwareIOModuleWriteRequest(),
                GetHardwareIOWriteRequest(),
                GetBacnetWriteRequest()
            }

            requests.AddRange(GetBindingWriteRequests())
            Return requests
        End Function

        ''' <summary>
        ''' The module request gets no attribute resolver, and it is the only request here
        ''' registered with GfxPackager as transient.
        ''' </summary>
        Private Function GetHardwareIOModuleWriteRequest() As IP2ConfigurationRequest
            ' The lambda reads ObjectToWrite when the resolver invokes it, not when it is created.
            ' It therefore registers the writer for the resource this Gfx writer holds at that
            ' moment.
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             ' Registering by runtime type makes the IO module
                                             ' writer serialize this resource within this request
                                             ' only.
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavIOModuleJsonWriter))
                                         End Sub

            Dim req As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteHardwareIOModule", writerResolverDelegate)
            GfxPackager.RegisterTransientRequest(req)
            Return req
        End Function

        Private Function GetHardwareIOWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavDiffPressureResourceHardwareIOJsonWriter))
                                         End Sub

            ' Each request gets its own JsonAttributeResolver, so the hardware IO and BACnet
            ' requests share no resolver state.
            Dim attributeResolver As New JsonAttributeResolver

            Return CreateConfigurationWriteRequest("WriteHardwareIO", writerResolverDelegate, attributeResolver)
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             ' Same resource type, different writer: this
                                             ' registration is what makes the BACnet request
                                             ' produce the BACnet-named JSON, with the raw
                                             ' cov-increment value.
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavDiffPressureResourceBacnetJsonWriter))
                                         End Sub

            Dim attributeResolver As New JsonAttributeResolver

            Return CreateConfigurationWriteRequest("WriteBacnet", writerResolverDelegate, attributeResolver)
        End Function

        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim bindingWriteRequest As New List(Of IP2ConfigurationRequest)
            ' The returned list always holds exactly one request. It is built from the binding
            ' named BacnetHardwareIO, with Nothing passed as the last argument.
            Dim binding As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetHardwareIO")
            Dim bindingWriteRequets As IP2ConfigurationRequest = MyBase.CreateConfigurationWriteRequest("WriteBacnetHardwareIOBinding", binding, Nothing)

            bindingWriteRequest.Add(bindingWriteRequets)
            Return bindingWriteRequest
        End Function

    End Class

#End Region

#Region "IP2VavActuatorPositionResource"

    ''' <summary>
    ''' Provides the JsonAttribute of the object passed into the GetPropertiesAttributes() method
    ''' </summary>
    Public Class IP2VavActuatorPositionResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        ''' <summary>
        ''' The same context constants and branching as the diff-pressure provider, here applied to
        ''' actuator position resources.
        ''' </summary>
        Public Const HardwareIOContext As String = "HardwareIO"
        Public Const BacnetContext As String = "Bacnet"

        Public ReadOnly Property ProviderContext As String

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        Public Sub New(providerContext As String)
            _ProviderContext = providerContext
        End Sub

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Base attributes come first, then units in every context, then one context mapping. A
        ''' container of another type gets only the base attributes.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim actuatorPositionResource As IP2VavActuatorPositionResource = TryCast(container, IP2VavActuatorPositionResource)

            If actuatorPositionResource IsNot Nothing Then
                propertyAttributes.AddAttribute(actuatorPositionResource.ObjectUnit, New JsonPropertyNameAttribute("units"))

                Select Case ProviderContext

                    Case HardwareIOContext
                        GetHardwareIOPropertiesAttributes(actuatorPositionResource, propertyAttributes)

                    Case BacnetContext
                        GetBacnetPropertiesAttributes(actuatorPositionResource, propertyAttributes)


                    Case Else
                        ' Any other context adds nothing beyond the base attributes and units.
                        Return

                End Select

            End If
        End Sub

        ''' <summary>
        ''' Hides broadcast, COV and alarm in the hardware IO payload and emits ObjectName as name.
        ''' </summary>
        Private Sub GetHardwareIOPropertiesAttributes(resource As IP2VavActuatorPositionResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <summary>
        ''' CovPeriod is written as cov-max-send-time here as well. The other properties get
        ''' hyphenated BACnet names.
        ''' </summary>
        Private Sub GetBacnetPropertiesAttributes(resource As IP2VavActuatorPositionResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("object-name"))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))
        End Sub
    End Class

    ''' <summary>
    ''' Its only members are the typed ObjectToWrite and CanWrite. Unlike the diff-pressure BACnet
    ''' writer, cov-increment is written by the base property writer.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavActuatorPositionResourceJsonAttributeProvider), IP2VavActuatorPositionResourceJsonAttributeProvider.BacnetContext)>
    Public Class IP2VavActuatorPositionResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        Public Shadows Property ObjectToWrite As IP2VavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavActuatorPositionResource)
            End Get
            Set(value As IP2VavActuatorPositionResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Names the actuator command provider with its BacnetContext. This writer itself only adds a
    ''' typed view and a type check.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavActuatorCommandResourceJsonAttributeProvider), IP2VavActuatorCommandResourceJsonAttributeProvider.BacnetContext)>
    Public Class IP2VavActuatorCommandResourceBacnetJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' The CType throws InvalidCastException if the base holds anything other than an actuator
        ''' command resource.
        ''' </summary>
        Public Shadows Property ObjectToWrite As IP2VavActuatorCommandResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavActuatorCommandResource)
            End Get
            Set(value As IP2VavActuatorCommandResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType)
        End Function
    End Class

    ''' <summary>
    ''' Hardware IO writer for actuator position. It writes the same module number, hardware key and
    ''' constant 0–10 V input configuration as the diff-pressure hardware IO writer.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2VavActuatorPositionResourceJsonAttributeProvider), IP2VavActuatorPositionResourceJsonAttributeProvider.HardwareIOContext)>
    Public Class IP2VavActuatorPositionResourceHardwareIOJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        Public Shadows Property ObjectToWrite As IP2VavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavActuatorPositionResource)
            End Get
            Set(value As IP2VavActuatorPositionResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteVirtualPropertiesToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            MyBase.WriteVirtualPropertiesToJObject(rootNode)
            WriteModuleNumberToJObject(rootNode)
            WriteInputConfigToJObject(rootNode)
        End Sub

        ''' <summary>
        ''' Keyed by hardware id, replacing the base key, as in the diff-pressure hardware IO
        ''' writer.
        ''' </summary>
        Protected Overrides Sub WriteKeyToJObject(rootNode As JContainer)

            Json.JsonTools.WriteElementValueFromPath(rootNode, "key", ObjectToWrite.GetHardwareId)
        End Sub

        ''' <summary>
        ''' The empty override keeps the base object identifier out of this payload.
        ''' </summary>
        Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As JContainer)
            'do nothing
        End Sub

        Private Sub WriteModuleNumberToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)
            ' Written as a string, not a number.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "module", ObjectToWrite.GetModuleNumber.ToString())
        End Sub

        Private Sub WriteInputConfigToJObject(rootNode As Newtonsoft.Json.Linq.JContainer)

            ' Same two-point table, (0,0) to (10,100). A signal of 2.5 therefore maps to 25 on the
            ' line between the points.
            Dim lookuptable As JArray = New JArray
            lookuptable.Add(
                    New JObject(
                    New JProperty("x", 0.0),
                    New JProperty("y", 0.0)
                    )
                )

            lookuptable.Add(
                        New JObject(
                        New JProperty("x", 10.0),
                        New JProperty("y", 100.0)
                        )
                    )

            'So here we are writing an array into a given property
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-interpretation", "Linear")
            ' This range, the table's x span and signal-high-limit all describe 0 to 10, and must
            ' change together.
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-type", "Voltage0To10Volts")
            Json.JsonTools.WriteElementValueFromPath(rootNode, "default-value", 0.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "lookup-table", lookuptable)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "maximum", 100.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "minimum", 0.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/reverse-action", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/use-filter", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/use-override", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/check-out-of-range", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/check-signal-fault", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "options/smooth-curve", False)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-offset", 0.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-low-limit", 0.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "signal-high-limit", 10.0)
            Json.JsonTools.WriteElementValueFromPath(rootNode, "offset", 0.0)

        End Sub

    End Class

    ''' <summary>
    ''' Builds the same ordered request sequence as the diff-pressure Gfx writer, with the actuator
    ''' position writers registered for the hardware IO and BACnet steps.
    ''' </summary>
    Public Class IP2VavActuatorPositionResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Shadows Property ObjectToWrite As IP2VavActuatorPositionResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavActuatorPositionResource)
            End Get
            Set(value As IP2VavActuatorPositionResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorPositionResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Three fixed requests in order, then the binding requests appended after them.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            'packaging order is critical, hence the use of collection initializer
            Dim requests As New List(Of IP2ConfigurationRequest) From {
                GetHardwareIOModuleWriteRequest(),
                GetHardwareIOWriteRequest(),
                GetBacnetWriteRequest()
            }

            requests.AddRange(GetBindingWriteRequests())
            Return requests
        End Function

        Private Function GetHardwareIOModuleWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             ' The lambda reads ObjectToWrite when invoked, and
                                             ' registers the shared IO module writer for this
                                             ' resource's runtime type.
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavIOModuleJsonWriter))
                                         End Sub

            ' Transient registration applies only to this module request.
            Dim req As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteHardwareIOModule", writerResolverDelegate)
            GfxPackager.RegisterTransientRequest(req)
            Return req
        End Function

        Private Function GetHardwareIOWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavActuatorPositionResourceHardwareIOJsonWriter))
                                         End Sub

            ' A separate resolver instance for each request.
            Dim attributeResolver As New JsonAttributeResolver

            Return CreateConfigurationWriteRequest("WriteHardwareIO", writerResolverDelegate, attributeResolver)
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavActuatorPositionResourceBacnetJsonWriter))
                                         End Sub

            Dim attributeResolver As New JsonAttributeResolver

            Return CreateConfigurationWriteRequest("WriteBacnet", writerResolverDelegate, attributeResolver)
        End Function

        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim bindingWriteRequest As New List(Of IP2ConfigurationRequest)
            ' One binding request, built from BacnetHardwareIO and appended after the three fixed
            ' requests.
            Dim binding As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetHardwareIO")
            Dim bindingWriteRequets As IP2ConfigurationRequest = MyBase.CreateConfigurationWriteRequest("WriteBacnetHardwareIOBinding", binding, Nothing)

            bindingWriteRequest.Add(bindingWriteRequets)
            Return bindingWriteRequest
        End Function

    End Class

#End Region


#Region "IP2VavActuatorCommandResource"

    ''' <summary>
    ''' Request sequence for actuator command resources. It differs from the other two Gfx writers
    ''' only in the hardware IO and BACnet writer types it registers.
    ''' </summary>
    Public Class IP2VavActuatorCommandResourceGfxJsonWriter
        Inherits IP2GfxConfigurableResourceJsonWriter

        Public Shadows Property ObjectToWrite As IP2VavActuatorCommandResource
            Get
                Return CType(MyBase.ObjectToWrite, IP2VavActuatorCommandResource)
            End Get
            Set(value As IP2VavActuatorCommandResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2VavActuatorCommandResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Same order: module, hardware IO, BACnet, then the binding requests.
        ''' </summary>
        Protected Overrides Function GetRequestsToPackage() As List(Of IP2ConfigurationRequest)
            'packaging order is critical, hence the use of collection initializer
            Dim requests As New List(Of IP2ConfigurationRequest) From {
                GetHardwareIOModuleWriteRequest(),
                GetHardwareIOWriteRequest(),
                GetBacnetWriteRequest()
            }

            requests.AddRange(GetBindingWriteRequests())
            Return requests
        End Function

        Private Function GetHardwareIOModuleWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             ' The IO module writer is the same type in all three
                                             ' Gfx writers for their first request.
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavIOModuleJsonWriter))
                                         End Sub

            ' Only the module request is registered as transient with GfxPackager.
            Dim req As IP2ConfigurationRequest = CreateConfigurationWriteRequest("WriteHardwareIOModule", writerResolverDelegate)
            GfxPackager.RegisterTransientRequest(req)
            Return req
        End Function

        Private Function GetHardwareIOWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             ' The hardware IO step registers the command-specific
                                             ' hardware IO writer for the resource's runtime type.
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavActuatorCommandResourceHardwareIOJsonWriter))
                                         End Sub

            Dim attributeResolver As New JsonAttributeResolver

            Return CreateConfigurationWriteRequest("WriteHardwareIO", writerResolverDelegate, attributeResolver)
        End Function

        Private Function GetBacnetWriteRequest() As IP2ConfigurationRequest
            Dim writerResolverDelegate = Sub(writerResolver As ObjectWrite.ObjectWriterResolver)
                                             ' The BACnet step uses the command BACnet writer,
                                             ' which has no property overrides.
                                             writerResolver.RegisterObjectWriter(ObjectToWrite.GetType, GetType(IP2VavActuatorCommandResourceBacnetJsonWriter))
                                         End Sub

            Dim attributeResolver As New JsonAttributeResolver

            Return CreateConfigurationWriteRequest("WriteBacnet", writerResolverDelegate, attributeResolver)
        End Function

        Private Function GetBindingWriteRequests() As List(Of IP2ConfigurationRequest)
            Dim bindingWriteRequest As New List(Of IP2ConfigurationRequest)
            ' The binding named BacnetHardwareIO, passed with Nothing as the last argument, as for
            ' the other two resources.
            Dim binding As Binding = ObjectToWrite.BindingManager.GetBinding("BacnetHardwareIO")
            Dim bindingWriteRequets As IP2ConfigurationRequest = MyBase.CreateConfigurationWriteRequest("WriteBacnetHardwareIOBinding", binding, Nothing)

            bindingWriteRequest.Add(bindingWriteRequets)
            Return bindingWriteRequest
        End Function

    End Class

#End Region

End Namespace
