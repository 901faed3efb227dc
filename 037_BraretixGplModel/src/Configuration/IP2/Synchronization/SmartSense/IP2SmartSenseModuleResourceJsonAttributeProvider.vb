' Supplies the per-property JSON attributes used when an IP2SmartSenseModuleResource is
' serialized. The attributes of the base provider are gathered first. The compilation data
' properties and the wake-up screen flag are then marked invisible, and the remaining properties
' get fixed kebab-case JSON names. IP2SmartSenseModuleResourceJsonWriter names this class in its
' ObjectAttributeProvider attribute, so these names are the ones that writer's AttributeResolver
' returns. When the resource has a device platform, the module type also gets an enum-member map,
' so its value is written in that platform's representation.
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Gpl.Model.Configuration.IP2.SmartSense
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization.SmartSense
    ''' <summary>
    ''' The attribute provider for the json serialization
    ''' </summary>
    Public Class IP2SmartSenseModuleResourceJsonAttributeProvider
        Inherits IPResourceJsonAttributeProvider

#Region "Implementation of IDynamicAttributeProvider"
        ''' <summary>
        ''' Get if the requested property type can be serialized
        ''' </summary>
        ''' <param name="objectType">The type of object requested</param>
        Public Overrides Function CanProvide(objectType As Type) As Boolean
            ' Returns true for the module resource type and any type derived from it, so this
            ' provider is not used for other objects.
            Return GetType(IP2SmartSenseModuleResource).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' Retrieve the attributes for the specified object
        ''' </summary>
        ''' <remarks>Override to be able to specify custom property attributes according to context</remarks>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            ' The inherited attributes are gathered first, so the entries added below are added on
            ' top of what the base provider set for the same properties.
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            ' TryCast gives Nothing for any other container, and then only the base attributes are
            ' kept.
            Dim typedObject = TryCast(container, IP2SmartSenseModuleResource)
            If typedObject IsNot Nothing Then
                ' The wake-up screen flag and every Compilation...Data property below are marked
                ' invisible, so none of them appears in the JSON output.
                propertyAttributes.AddAttribute(typedObject.CanUseWakeUpScreen, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationBLEProfileData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationConfigurationParametersData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationCustomActionsData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationCustomImagesData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationDefinitionsData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationGroupDefinitionsData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationLanguagesData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationLayoutsData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationSystemRegistersData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationValuesData, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(typedObject.CompilationValueRegistersData, New JsonVisibleAttribute(False))

                ' The remaining properties map to fixed JSON names. For example, MacAddress is
                ' written under "subnet-id" and LuxOffset under "sensor-lux-offset".
                propertyAttributes.AddAttribute(typedObject.Configuration, New JsonPropertyNameAttribute("configuration"))
                propertyAttributes.AddAttribute(typedObject.ObjectName, New JsonPropertyNameAttribute("name"))
                propertyAttributes.AddAttribute(typedObject.ObjectDescription, New JsonPropertyNameAttribute("description"))
                propertyAttributes.AddAttribute(typedObject.SensorTemperatureOffset, New JsonPropertyNameAttribute("sensor-temperature-offset"))
                propertyAttributes.AddAttribute(typedObject.SensorHumidityOffset, New JsonPropertyNameAttribute("sensor-humidity-offset"))
                propertyAttributes.AddAttribute(typedObject.LuxOffset, New JsonPropertyNameAttribute("sensor-lux-offset"))
                propertyAttributes.AddAttribute(typedObject.MacAddress, New JsonPropertyNameAttribute("subnet-id"))
                ' ModelType gets its JSON name here and can also receive an enum map attribute
                ' below, so both attributes are registered for the same property.
                propertyAttributes.AddAttribute(typedObject.ModelType, New JsonPropertyNameAttribute("module-type"))

                Dim platform = typedObject.DevicePlatform

                ' Without a device platform no enum map is added, and ModelType keeps only its
                ' "module-type" name.
                If platform IsNot Nothing Then
                    Dim enummap = platform.DefaultEnumMemberRepresentationMapper
                    ' The map is taken from the platform's default mapper and is chosen by the
                    ' enum type of ModelType's current value.
                    propertyAttributes.AddAttribute(typedObject.ModelType, New JsonEnumMemberRepresentationMapAttribute(enummap.GetMap(typedObject.ModelType.ValueType)))
                End If

            End If

        End Sub
#End Region

    End Class

End Namespace
