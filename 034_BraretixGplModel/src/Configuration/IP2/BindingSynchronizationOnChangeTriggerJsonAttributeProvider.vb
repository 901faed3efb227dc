' Sets the JSON layout of an OnChange trigger: the name is hidden, and MinSyncTime is written
' under the key min-sync-time. The base trigger provider runs first.
' BindingSynchronizationOnChangeTriggerJsonWriter names this provider and then adds a type value
' of OnChange beside these properties.
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Defines which attributes are visible when a BindingSynchronizationOnChangeTrigger object is written in JSON format.
  ''' </summary>
  Public Class BindingSynchronizationOnChangeTriggerJsonAttributeProvider
    Inherits BindingSynchronizationTriggerJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(BindingSynchronizationOnChangeTrigger).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      ' Inherited trigger attributes come first, then the OnChange-specific ones.
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      Dim binding = TryCast(container, BindingSynchronizationOnChangeTrigger)
      If binding IsNot Nothing Then
        propertyAttributes.AddAttribute(binding.Name, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(binding.MinSyncTime, New JsonPropertyNameAttribute("min-sync-time"))
      End If
    End Sub

  End Class
End Namespace
