' Tags an enum field with a resource type; NLightFeatureHelper reads it by reflection to link a
' feature with its resource class.
Imports System


Namespace Model.Configuration.IP.NLight

   <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
   Public Class MapToResourceAttribute
      Inherits Attribute

      Private m_ResourceType As Type

      Public ReadOnly Property ResourceType As Type
         Get
            Return m_ResourceType
         End Get
      End Property

      Public Sub New(resourceType As Type)
         m_ResourceType = resourceType
      End Sub

   End Class
End Namespace
