' Sets the JSON names and visibility of IP2EnOceanDeviceResource properties on top of the generic
' IP resource attributes. Both IP2EnOceanDeviceResourceJsonReader and
' IP2EnOceanDeviceResourceJsonWriter name this provider, so the keys set here are the same for
' reading and for writing.
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.IP2ConfigurationSynchronizationArea
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP2.Synchronization.EnOcean
''' <summary>
''' IIO Json Attribute Provider for the Enocean Device
''' </summary>
Public Class IP2EnOceanDeviceResourceJsonAttributeProvider
    Inherits IPResourceJsonAttributeProvider

#Region "Overrides Methods"

    ''' <inheritdoc/>
    Public Overrides Function CanProvide(ByVal objectType As System.Type) As Boolean
        Return GetType(IP2EnOceanDeviceResource).IsAssignableFrom(objectType)
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        ' Runs first, so the generic IP resource attributes are in place before the EnOcean ones
        ' are added.
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim deviceResource As IP2EnOceanDeviceResource = TryCast(container, IP2EnOceanDeviceResource)

        If deviceResource IsNot Nothing Then
            ' ControllerSpecific and RepeatTime are left out of the JSON. ObjectName is sent under
            ' key, the same key the point provider uses for point names.
            propertyAttributes.AddAttribute(deviceResource.ControllerSpecific, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(deviceResource.RepeatTime, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(deviceResource.ObjectName, New JsonPropertyNameAttribute("key"))
            propertyAttributes.AddAttribute(deviceResource.DeviceId, New JsonPropertyNameAttribute("device-id"))
            propertyAttributes.AddAttribute(deviceResource.DeviceType, New JsonPropertyNameAttribute("device-type"))
            propertyAttributes.AddAttribute(deviceResource.MaxReceiveTime, New JsonPropertyNameAttribute("max-receive-time"))

            ' Points gets two attributes, its key and an array form. The reader also accepts the
            ' points as an object keyed by point name.
            propertyAttributes.AddAttribute(deviceResource.Points, New JsonPropertyNameAttribute("points"))
            propertyAttributes.AddAttribute(deviceResource.Points, New JsonCollectionRepresentationAttribute(JsonCollectionRepresentation.AsArray))
        End If
    End Sub

#End Region

End Class
End Namespace
