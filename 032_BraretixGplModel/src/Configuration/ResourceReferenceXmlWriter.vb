' Writes ResourceReference objects to XML through the base component writer. It changes two
' things: properties of a reference that is not effectively enabled are skipped, and the resource
' type name is written as a device name.
Imports System.Reflection
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml

Namespace Configuration

  Public Class ResourceReferenceXmlWriter
    Inherits ComponentXmlWriter

#Region "Properties"

    Public Shadows Property ObjectToWrite As ResourceReference
      Get
        Return CType(MyBase.ObjectToWrite, ResourceReference)
      End Get
      Set(value As ResourceReference)
        MyBase.ObjectToWrite = value
      End Set
    End Property

    Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As XmlTypeNameResolver
      Get
        ' A new resolver is created on each read and is bound to the assembly that holds this
        ' writer.
        Return New XmlTypeNameResolver(Assembly.GetExecutingAssembly())
      End Get
    End Property

#End Region

    Public Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(ResourceReference).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Overrides the default behavior with regards to the ResourceReference binding
    ''' </summary>
    Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)

      ' The check runs once per property, so a disabled reference gets none of its properties
      ' written.
      If Not ObjectToWrite.EffectiveEnabled Then
        Return
      End If

      ' This is a reference comparison with the property object itself. The stored type name is
      ' resolved to a type, and that type's device name is written in its place.
      If prop Is ObjectToWrite.ResourceTypeName Then

        Dim resourceType = ObjectToWrite.GetResourceType(ObjectToWrite.ResourceTypeName.Value)
        Dim deviceName = ObjectToWrite.GetResourceTypeDeviceName(resourceType)

        XmlTools.SetAttributeValue(XmlTools.NormalizeAttributeName(XmlAttributeResolver.GetXmlPropertyName(prop)), node, deviceName)

      Else

        MyBase.WritePropertyToXmlNode(prop, node)

      End If
    End Sub

  End Class

End Namespace
