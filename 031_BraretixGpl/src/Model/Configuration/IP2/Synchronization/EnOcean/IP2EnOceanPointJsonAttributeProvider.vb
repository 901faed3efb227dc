' Sets the JSON names and visibility of IP2EnOceanPoint properties for the point reader.
' IP2EnOceanDeviceResourceJsonReader also creates an instance directly to find the key under which
' array items name their point.
Imports Braretix.Gpl.Model.Configuration.IP2.EnOcean
Imports Braretix.Gpl.Model.Configuration.IP2.IP2ConfigurationSynchronizationArea
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP2.Synchronization.EnOcean
''' <summary>
''' IIO Json Attribute Provider for the Enocean Point
''' </summary>
Public Class IP2EnOceanPointJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

#Region "Overrides Methods"

    ''' <inheritdoc/>
    Public Overrides Function CanProvide(ByVal objectType As System.Type) As Boolean
        Return GetType(IP2EnOceanPoint).IsAssignableFrom(objectType)
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub GetPropertiesAttributes(ByVal container As IObjectPropertyContainer, ByVal propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)

        Dim enOceanPoint As IP2EnOceanPoint = TryCast(container, IP2EnOceanPoint)

        If enOceanPoint IsNot Nothing Then
            ' Id and ResourceReference stay out of the JSON, so they are neither written nor read
            ' for a point.
            propertyAttributes.AddAttribute(enOceanPoint.Id, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(enOceanPoint.ResourceReference, New JsonVisibleAttribute(False))

            ' Name maps to key, the same key the device resource uses for its own name. The device
            ' reader matches array items by this key.
            propertyAttributes.AddAttribute(enOceanPoint.Name, New JsonPropertyNameAttribute("key"))
            ' The remaining properties get hyphenated lowercase keys; for example, MinValue and
            ' MaxValue become min-range and max-range.
            propertyAttributes.AddAttribute(enOceanPoint.Offset, New JsonPropertyNameAttribute("offset"))
            propertyAttributes.AddAttribute(enOceanPoint.Default, New JsonPropertyNameAttribute("default-value"))
            propertyAttributes.AddAttribute(enOceanPoint.MinValue, New JsonPropertyNameAttribute("min-range"))
            propertyAttributes.AddAttribute(enOceanPoint.MaxValue, New JsonPropertyNameAttribute("max-range"))
            propertyAttributes.AddAttribute(enOceanPoint.Options, New JsonPropertyNameAttribute("options"))
            propertyAttributes.AddAttribute(enOceanPoint.Range, New JsonPropertyNameAttribute("range"))
        End If

    End Sub

#End Region

End Class
End Namespace
