' Maps the options of a control element synchronization to JSON: the name is hidden, the write
' priority is written as write-priority, and the three sync flags become the short keys value,
' priorities and out-of-service. ControlElementSynchronizationOptionsJsonWriter refers to this
' provider.
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Defines which attributes are visible when a ControlElementSynchronizationOptions object is written in JSON format.
  ''' </summary>
  Public Class ControlElementSynchronizationOptionsJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      ' Derived option types match as well.
      Return GetType(ControlElementSynchronizationOptions).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      ' Base attributes go in first, and the option keys are added on top.
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      Dim binding = TryCast(container, ControlElementSynchronizationOptions)
      If binding IsNot Nothing Then
        propertyAttributes.AddAttribute(binding.Name, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(binding.WritePriority, New JsonPropertyNameAttribute("write-priority"))
        ' The Sync prefix is dropped in the JSON keys, so SyncValue appears as value.
        propertyAttributes.AddAttribute(binding.SyncValue, New JsonPropertyNameAttribute("value"))
        propertyAttributes.AddAttribute(binding.SyncPriorities, New JsonPropertyNameAttribute("priorities"))
        propertyAttributes.AddAttribute(binding.SyncOutOfService, New JsonPropertyNameAttribute("out-of-service"))
      End If
    End Sub

  End Class

End Namespace
