' Hides the Name property of every synchronization trigger in JSON output.
' BindingSynchronizationTriggerJsonWriter refers to this provider, and the OnChange provider
' builds on it.
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2
  ''' <summary>
  ''' Defines which attributes are visible when a BindingSynchronizationTrigger object is written in JSON format.
  ''' </summary>
  Public Class BindingSynchronizationTriggerJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      ' Derived triggers, such as the OnChange trigger, also match.
      Return GetType(BindingSynchronizationTrigger).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      ' Base component attributes are kept, and the hidden name is added on top.
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      Dim binding = TryCast(container, BindingSynchronizationTrigger)
      If binding IsNot Nothing Then
        propertyAttributes.AddAttribute(binding.Name, New JsonVisibleAttribute(False))
      End If
    End Sub

  End Class
End Namespace
