' Supplies JSON attributes for IP2NetworkValueRemoteProperty containers. After the base provider's
' attributes are added, it marks Name and Identifier as not JSON-visible. It also gives Name,
' DataType, Operation, FallbackValue and Synchronized fixed JSON property names.
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization

  Public Class IP2NetworkValueRemotePropertyJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As System.Type) As Boolean
      Return GetType(IP2NetworkValueRemoteProperty).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As Braretix.Shared.Properties.IObjectPropertyContainer, propertyAttributes As Braretix.Shared.Properties.DynamicAttributesDictionary(Of Braretix.Shared.Properties.ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      ' TryCast leaves any other container with only the base attributes.
      Dim remotePropertyProperty As IP2NetworkValueRemoteProperty = TryCast(container, IP2NetworkValueRemoteProperty)

      If remotePropertyProperty IsNot Nothing Then
        propertyAttributes.AddAttribute(remotePropertyProperty.Name, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(remotePropertyProperty.Identifier, New JsonVisibleAttribute(False))

        ' Name receives both a hidden attribute and the JSON name "name". How the two combine is
        ' decided by the dictionary and the serializer.
        propertyAttributes.AddAttribute(remotePropertyProperty.Name, New JsonPropertyNameAttribute("name"))
        propertyAttributes.AddAttribute(remotePropertyProperty.DataType, New JsonPropertyNameAttribute("type"))
        propertyAttributes.AddAttribute(remotePropertyProperty.Operation, New JsonPropertyNameAttribute("operation"))
        propertyAttributes.AddAttribute(remotePropertyProperty.FallbackValue, New JsonPropertyNameAttribute("fallback-value"))
        propertyAttributes.AddAttribute(remotePropertyProperty.Synchronized, New JsonPropertyNameAttribute("sync-on-present-value-change"))
      End If
    End Sub
  End Class

End Namespace
