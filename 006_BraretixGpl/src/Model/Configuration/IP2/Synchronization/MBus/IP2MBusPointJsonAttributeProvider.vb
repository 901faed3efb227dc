' Supplies the JSON attributes that IP2MBusPointJsonReader and IP2MBusPointJsonWriter both use
' through their ObjectAttributeProvider attribute. It hides some point properties, gives the rest
' their JSON key names and attaches a value map for the unit enum. Vif and Vife share the "vib"
' key, which is read as one combined string and written as a virtual property. The unit map comes
' from the platform of the device that owns the point, so it depends on where the point sits in
' the model.
Imports Braretix.Gpl.Model.Configuration.IP.MBus
Imports Braretix.Gpl.Model.Configuration.IP2.MBus
Imports Braretix.Gpl.Model.Configuration.IP.JSon.Synchronization
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP2.Synchronization.MBus

    Public Class IP2MBusPointJsonAttributeProvider
        Inherits ComponentJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As Type) As Boolean
            Return GetType(IP2MBusPoint).IsAssignableFrom(objectType)
        End Function

        ''' <summary>
        ''' The base attributes are added first, then the point-specific ones. A container that is
        ''' not an IP2MBusPoint receives only the base attributes.
        ''' </summary>
        Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim point = TryCast(container, IP2MBusPoint)
            If point IsNot Nothing Then

                ' Id, Unit and AdditionalInfo are marked not visible, so they are neither read nor
                ' written.
                propertyAttributes.AddAttribute(point.Id, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(point.Unit, New JsonVisibleAttribute(False))
                propertyAttributes.AddAttribute(point.AdditionalInfo, New JsonVisibleAttribute(False))

                propertyAttributes.AddAttribute(point.Index,
                                                New JsonPropertyNameAttribute("index"))
                propertyAttributes.AddAttribute(point.Name,
                                                New JsonPropertyNameAttribute("key"))
                propertyAttributes.AddAttribute(point.FunctionField,
                                                New JsonPropertyNameAttribute("function-field"))
                propertyAttributes.AddAttribute(point.Tariff,
                                                New JsonPropertyNameAttribute("tariff"))
                propertyAttributes.AddAttribute(point.StorageNumber,
                                                New JsonPropertyNameAttribute("storage-number"))
                propertyAttributes.AddAttribute(point.DeviceSubunit,
                                                New JsonPropertyNameAttribute("device-sub-unit"))
                ' Vif and Vife both map to "vib". The reader takes the first two characters for
                ' Vif and the rest for Vife, and the writer joins them back together.
                propertyAttributes.AddAttribute(point.Vif, New JsonPropertyNameAttribute("vib"))
                propertyAttributes.AddAttribute(point.Vife, New JsonPropertyNameAttribute("vib"))
                propertyAttributes.AddAttribute(point.VifeUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(point.Multiplier,
                                                New JsonPropertyNameAttribute("multiplier"))


                ' The enum map is added only when an owning IP2MBusDeviceResource is found. A
                ' detached point still has its "units" name but no value map.
                Dim owningResource = point.NearestOwner(Of IP2MBusDeviceResource)()
                If owningResource IsNot Nothing Then
                    Dim mapper = owningResource.DevicePlatform.DefaultEnumMemberRepresentationMapper
                    propertyAttributes.AddAttribute(point.VifeUnit, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(point.VifeUnit.ValueType)))
                End If
            End If
        End Sub
    End Class

End Namespace
