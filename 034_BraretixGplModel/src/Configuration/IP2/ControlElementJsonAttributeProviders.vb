' Maps IP2 control element bindings and their synchronizations to JSON. Each provider claims its
' type and any subclass through CanProvide. The synchronization provider keeps the base attributes
' and adds JSON key names for the triggers and options.
#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.Serialization

Imports Braretix.Gpl.Model.Configuration.Import
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.IP2.Resource.Extensions
Imports Braretix.Gpl.Model.Configuration.IP2.Synchronization
Imports Braretix.Gpl.Model.Platforms
Imports Braretix.Gpl.Model.Platforms.IP2
Imports Braretix.Gpl.Model.Platforms.IP2.DeviceTemplates
Imports Braretix.Gpl.Model.Shapes.Blocks.IP2
Imports Braretix.Network.Data
Imports Braretix.Shared.Identity
Imports Braretix.Shared.ObjectRead.Json
Imports Braretix.Shared.ObjectWrite.Json
Imports Braretix.Shared.Properties

#End Region ' Imports

Namespace Configuration.IP2

#Region "JSON Attributes Provider"

   Public Class ControlElementBindingJsonAttributeProvider
      Inherits BindingJsonAttributeProvider

      ''' <summary>
      ''' IsAssignableFrom accepts ControlElementBinding and its subclasses, and returns False for
      ''' any other type.
      ''' </summary>
      Public Overrides Function CanProvide(objectType As Type) As Boolean
         Return GetType(ControlElementBinding).IsAssignableFrom(objectType)
      End Function

   End Class ' ControlElementBindingJsonAttributeProvider

   Public Class ControlElementSynchronizationJsonAttributeProvider
      Inherits BindingSynchronizationJsonAttributeProvider

      Public Overrides Function CanProvide(objectType As Type) As Boolean
         Return GetType(ControlElementSynchronization).IsAssignableFrom(objectType)
      End Function

      Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
         ' The base attributes are added first, so the two names below come on top of whatever the
         ' base provider sets.
         MyBase.GetPropertiesAttributes(container, propertyAttributes)

         ' For any other container, TryCast gives Nothing and only the base attributes remain.
         Dim synchronization As ControlElementSynchronization = TryCast(container, ControlElementSynchronization)
         If synchronization IsNot Nothing Then
            ' These are the JSON keys the triggers list and the options are read and written
            ' under.
            propertyAttributes.AddAttribute(synchronization.Triggers, New JsonPropertyNameAttribute("triggers"))
            propertyAttributes.AddAttribute(synchronization.Options, New JsonPropertyNameAttribute("options"))
         End If
      End Sub ' GetPropertiesAttributes

   End Class ' ControlElementSynchronizationJsonAttributeProvider

#End Region ' JSON Attributes Provider

End Namespace
