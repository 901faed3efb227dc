' Lets the discovery start reply be read from JSON. The attribute provider renames JobId to "job",
' so a body such as {"job": "abc"} sets JobId to "abc". The reader is tied to this provider by an
' attribute and claims the reply type and its subclasses.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectRead
Imports Braretix.Shared.ObjectRead.Json

Namespace Configuration.IP2
#Region "IP2DaliControlGearDiscoveryResponseJsonAttributeProvider"

  Public Class IP2DaliControlGearDiscoveryResponseJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

#Region "IObjectJsonWriterAttributesProvider"

    ''' <summary>
    ''' Limits this provider to the discovery response and types derived from it.
    ''' </summary>
    Public Overloads Overrides Function CanProvide(objectType As Type) As Boolean
      Return GetType(IP2DaliControlGearDiscoveryResponse).IsAssignableFrom(objectType)
    End Function

    ''' <summary>
    ''' Starts from the component attributes and adds only the JSON name for JobId. Containers of
    ''' other types keep the base attributes unchanged.
    ''' </summary>
    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
      MyBase.GetPropertiesAttributes(container, propertyAttributes)

      Dim discoverResp = TryCast(container, IP2DaliControlGearDiscoveryResponse)
      If discoverResp IsNot Nothing Then
        propertyAttributes.AddAttribute(discoverResp.JobId, New JsonPropertyNameAttribute("job"))
      End If
    End Sub

#End Region

  End Class

#End Region

#Region "IP2DaliControlGearDiscoveryResponseJsonReader"

  ''' <summary>
  ''' Named by the ObjectJsonReader attribute on IP2DaliControlGearDiscoveryResponse, so
  ''' ReadFromJson uses it for that class.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2DaliControlGearDiscoveryResponseJsonAttributeProvider))>
  Public Class IP2DaliControlGearDiscoveryResponseJsonReader
    Inherits ComponentJsonReader

#Region "Properties"

    Public Overloads Property ObjectToRead As IP2DaliControlGearDiscoveryResponse
      Get
        Return CType(MyBase.ObjectToRead, IP2DaliControlGearDiscoveryResponse)
      End Get
      Set(value As IP2DaliControlGearDiscoveryResponse)
        MyBase.ObjectToRead = value
      End Set
    End Property

#End Region

#Region "IObjectJsonReader"

    Public Overloads Overrides Function CanRead(objectType As Type) As Boolean
      Return GetType(IP2DaliControlGearDiscoveryResponse).IsAssignableFrom(objectType)
    End Function

#End Region

  End Class

#End Region

End Namespace
