' Controls how a sunblind output object resource appears in JSON by attaching visibility,
' property-name and enum-map attributes to its properties, and writes that resource through a
' writer bound to one provider context. The provider first applies the base class's attributes,
' then the attributes shared by every context. It then picks by ProviderContext:
' SunblindOutputObject hides the broadcast, COV and alarm properties and renames ObjectName to
' "name", while Bacnet makes those properties visible. The writer is tied to the provider in the
' SunblindOutputObject context and overrides its base writer's key and object-identifier steps
' with empty bodies.
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
    ''' <summary>
    ''' A <see cref="JsonAttributeProvider"/> for the <see cref="IP2BacnetSunblindOutputObjectResource"/>.
    ''' </summary>
    Public Class IP2SunblindOutputObjectResourceJsonAttributeProvider
        Inherits IP2ObjectResourceJsonAttributeProvider

        ''' <summary>
        ''' These are context keys compared against ProviderContext in GetPropertiesAttributes; this
        ''' one is also passed by the writer's ObjectAttributeProvider attribute below.
        ''' </summary>
        Public Const SunblindOutputObjectContext As String = "SunblindOutputObject"
        Public Const BacnetContext As String = "Bacnet"

        ''' <summary>
        ''' Gets the provider that is actually handling the property.
        ''' </summary>
        ''' <remarks>
        ''' This is used when directly accessing the properties of that provider.
        ''' </remarks>
        Public ReadOnly Property ProviderContext As String

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <remarks>
        ''' Context is not set.
        ''' </remarks>
        Public Sub New()
            ' An empty context matches neither case in GetPropertiesAttributes, so only the base
            ' and shared attributes are added.
            Me.New(String.Empty)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="providerContext"/>
        Public Sub New(providerContext As String)
            Me.ProviderContext = providerContext
        End Sub

        ''' <inheritdoc/>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            ' IsAssignableFrom also accepts subclasses of the resource type.
            Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)
            ' Containers of any other type get only the base class attributes.
            Dim resource As IP2BacnetSunblindOutputObjectResource = TryCast(container, IP2BacnetSunblindOutputObjectResource)
            If (resource IsNot Nothing) Then
                propertyAttributes.AddAttribute(resource.ObjectName, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(resource.OutputObjectType, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonVisibleAttribute(True))
                propertyAttributes.AddAttribute(resource.DefaultValue, New JsonVisibleAttribute(False))


                propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonPropertyNameAttribute("broadcast-mode"))
                propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonPropertyNameAttribute("cov-min-send-time"))
                ' CovPeriod is emitted under the name cov-max-send-time.
                propertyAttributes.AddAttribute(resource.CovPeriod, New JsonPropertyNameAttribute("cov-max-send-time"))
                propertyAttributes.AddAttribute(resource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))

                ' ObjectUnit ends up with three attributes: visible, named units, and the enum map
                ' added below.
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(resource.DefaultValue, New JsonPropertyNameAttribute("default-value"))

                propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))

                ' The enum map comes from the resource's device platform, so a resource whose
                ' DevicePlatform is Nothing raises NullReferenceException here.
                Dim enumMemberRepresentationMapper = resource.DevicePlatform.DefaultEnumMemberRepresentationMapper
                propertyAttributes.AddAttribute(resource.ObjectUnit, New JsonEnumMemberRepresentationMapAttribute(enumMemberRepresentationMapper.GetMap(resource.ObjectUnit.ValueType)))

                ' Context-specific attributes are added after the shared ones; a ProviderContext
                ' equal to neither constant adds nothing further.
                Select Case ProviderContext

                    Case SunblindOutputObjectContext
                        GetSunblindOutputObjectPropertiesAttributes(resource, propertyAttributes)

                    Case BacnetContext
                        GetBacnetPropertiesAttributes(resource, propertyAttributes)

                End Select
            End If
        End Sub

        ''' <summary>
        ''' This is the sunblind-object view: broadcast, COV and alarm settings are hidden, and the
        ''' object name is written as name.
        ''' </summary>
        Private Sub GetSunblindOutputObjectPropertiesAttributes(resource As IP2BacnetSunblindOutputObjectResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(False))

            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
        End Sub

        ''' <summary>
        ''' This is the BACnet view: the same broadcast, COV and alarm properties are made visible,
        ''' under the names given in the shared step; ObjectName keeps its default name here.
        ''' </summary>
        Private Sub GetBacnetPropertiesAttributes(resource As IP2BacnetSunblindOutputObjectResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            propertyAttributes.AddAttribute(resource.BroadcastMode, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovMinSendTime, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovPeriod, New JsonVisibleAttribute(True))
            propertyAttributes.AddAttribute(resource.CovIncrement, New JsonVisibleAttribute(True))

            propertyAttributes.AddAttribute(resource.AlarmProperty, New JsonVisibleAttribute(True))
        End Sub

    End Class

    ''' <summary>
    ''' A <see cref="ObjectJsonWriter"/> that serializes a <see cref="IP2BacnetSunblindOutputObjectResource"/> in the GFX API response format.
    ''' </summary>
    <ObjectAttributeProvider(GetType(IP2SunblindOutputObjectResourceJsonAttributeProvider), IP2SunblindOutputObjectResourceJsonAttributeProvider.SunblindOutputObjectContext)>
    Public Class IP2SunblindOutputObjectResourceJsonWriter
        Inherits IP2ObjectResourceBacnetJsonWriter

        ''' <summary>
        ''' Gets or sets the resource to serialize.
        ''' </summary>
        Public Overloads Property ObjectToWrite As IP2BacnetSunblindOutputObjectResource
            Get
                ' CType raises InvalidCastException if the base property holds an object of
                ' another type.
                Return CType(MyBase.ObjectToWrite, IP2BacnetSunblindOutputObjectResource)
            End Get
            Set(value As IP2BacnetSunblindOutputObjectResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <inheritdoc/>
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(IP2BacnetSunblindOutputObjectResource).IsAssignableFrom(objectType)
        End Function

        Protected Overrides Sub WriteKeyToJObject(rootNode As JContainer)
            'We don't write any keys here for this object.
        End Sub

        Protected Overrides Sub WriteObjectIdentifierToJObject(rootNode As JContainer)
            'We don't write the object-identifier for this ObjectInstance.
        End Sub

    End Class

End Namespace
