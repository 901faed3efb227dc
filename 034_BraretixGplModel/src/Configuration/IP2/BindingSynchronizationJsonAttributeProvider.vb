' Hides the Name property of any BindingSynchronization when it is written to JSON.
' BindingSynchronizationJsonWriter refers to this provider, and
' PropertySynchronizationJsonAttributeProvider extends it with its own keys.
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Defines which attributes are visible when a BindingSynchronization object is written in JSON format.
  ''' </summary>
  Public Class BindingSynchronizationJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      ' Derived synchronization types, such as ControlElementSynchronization, match too.
      Return GetType(BindingSynchronization).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      ' Other containers keep only the base attributes.
      Dim binding = TryCast(container, BindingSynchronization)
      If binding IsNot Nothing Then
        propertyAttributes.AddAttribute(binding.Name, New JsonVisibleAttribute(False))
      End If
    End Sub

  End Class
End Namespace
