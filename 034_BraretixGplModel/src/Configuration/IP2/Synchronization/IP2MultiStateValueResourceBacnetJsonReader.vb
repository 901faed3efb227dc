' Maps multi-state value resources to JSON on top of the object-value resource provider and
' reader. The provider renames DefaultValue to "default-value". The reader rebuilds the resource
' format from the state texts read from the root node. It does this only when the current format
' is absent, Boolean or Enum, which leaves any other format kind unchanged.
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Shapes.Blocks
Imports Braretix.Shared.Properties
Imports Newtonsoft.Json.Linq

Namespace Configuration.IP2.Synchronization
  Public Class IP2MultiStateValueResourceJsonAttributeProvider
    Inherits IP2ObjectValueResourceJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(IP2BacnetMultiStateValueResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      Dim source = TryCast(container, IP2BacnetMultiStateValueResource)
      If source IsNot Nothing Then
        ' The writer also uses this provider, so this key name applies to both directions.
        propertyAttributes.AddAttribute(source.DefaultValue, New JsonPropertyNameAttribute("default-value"))
      End If
    End Sub
  End Class
  <ObjectAttributeProvider(GetType(IP2MultiStateValueResourceJsonAttributeProvider))>
  Public Class IP2MultiStateValueResourceBacnetJsonReader
    Inherits IP2ObjectValueResourceBacnetJsonReader

    Public Shadows Property ObjectToRead As IP2BacnetMultiStateValueResource
      Get
        Return DirectCast(MyBase.ObjectToRead, IP2BacnetMultiStateValueResource)
      End Get
      Set(value As IP2BacnetMultiStateValueResource)
        MyBase.ObjectToRead = value
      End Set
    End Property

    Public Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(IP2BacnetMultiStateValueResource).IsAssignableFrom(objectType)
    End Function

    Protected Overrides Sub ReadFormatFromJContainer(rootNode As JContainer)
      ' The base helpers chain here: ReadStateTexts extracts the texts from the root node, and
      ' ReadFormatFromStateTexts turns them into the resource format.
      ReadFormatFromStateTexts(ReadStateTexts(rootNode))
    End Sub

    ''' <summary>
    ''' This guard keeps a format of any kind other than Boolean or Enum. Example: with an
    ''' EnumFormat it returns True and the format is re-read; with any other set format it returns
    ''' False.
    ''' </summary>
    Protected Overrides Function ShouldReadFormat() As Boolean
      Return ObjectToRead.ResourceFormat Is Nothing OrElse
             TypeOf ObjectToRead.ResourceFormat Is BooleanFormat OrElse
             TypeOf ObjectToRead.ResourceFormat Is EnumFormat
    End Function
  End Class
End Namespace
