' Tells the component JSON writer how a Binding's properties appear: the name is hidden, and the
' key, both elements, the init direction and the two sync directions get hyphenated JSON keys.
' BindingJsonWriter names this provider in its ObjectAttributeProvider attribute.
' PropertyBindingJsonAttributeProvider inherits it, so property bindings get the same keys.
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Defines which attributes are visible when a Binding object is written in JSON format.
  ''' </summary>
  Public Class BindingJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    ''' <summary>
    ''' IsAssignableFrom makes derived bindings such as ControlElementBinding match as well.
    ''' </summary>
    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(Binding).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      ' Base attributes are registered first, and the binding-specific ones are added afterwards.
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      ' Containers that are not bindings get only the base attributes.
      Dim binding = TryCast(container, Binding)
      If binding IsNot Nothing Then
        propertyAttributes.AddAttribute(binding.Name, New JsonVisibleAttribute(False))
        propertyAttributes.AddAttribute(binding.Id, New JsonPropertyNameAttribute("key"))
        propertyAttributes.AddAttribute(binding.ElementA, New JsonPropertyNameAttribute("element-a"))
        propertyAttributes.AddAttribute(binding.ElementB, New JsonPropertyNameAttribute("element-b"))
        propertyAttributes.AddAttribute(binding.InitDirection, New JsonPropertyNameAttribute("initialize"))
        propertyAttributes.AddAttribute(binding.SyncAToB, New JsonPropertyNameAttribute("sync-a-to-b"))
        propertyAttributes.AddAttribute(binding.SyncBToA, New JsonPropertyNameAttribute("sync-b-to-a"))
      End If
    End Sub

  End Class
End Namespace
