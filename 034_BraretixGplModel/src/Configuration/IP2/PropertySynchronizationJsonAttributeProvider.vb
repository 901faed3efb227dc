' Adds the JSON key triggers for the Triggers property of a PropertySynchronization, on top of the
' hidden name from its base provider. PropertySynchronizationJsonReader and
' PropertySynchronizationJsonWriter both name this provider, so they share one key set.
Imports System.ComponentModel
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Defines which attributes are visible when an object is written in JSON format.
  ''' </summary>
  Public Class PropertySynchronizationJsonAttributeProvider
    Inherits BindingSynchronizationJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(PropertySynchronization).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      ' Other containers get only the base attributes.
      Dim synchronization As PropertySynchronization = TryCast(container, PropertySynchronization)
      If synchronization IsNot Nothing Then
        propertyAttributes.AddAttribute(synchronization.Triggers, New JsonPropertyNameAttribute("triggers"))
      End If

    End Sub

  End Class
End Namespace
