' Wires the request parameters to the component JSON writing pipeline. The writer names its
' attribute provider through an attribute, and the provider adds nothing to the inherited
' component behaviour.
Imports Braretix.Gpl.Model.Configuration.IP2
Imports Braretix.Shared.Properties
Imports Braretix.Shared.ObjectWrite
Imports Braretix.Shared.ObjectWrite.Json

Namespace Configuration.IP2

#Region "IP2DaliControlGearDiscoveryRequestParametersJsonAttributeProvider"

  Partial Class IP2DaliControlGearDiscoveryRequestParametersJsonAttributeProvider
    Inherits ComponentJsonAttributeProvider

  End Class

#End Region

#Region "IP2DaliControlGearDiscoveryRequestParametersJsonWriter"

  ''' <summary>
  ''' Chosen for the parameters class by its ObjectJsonWriter attribute. Its properties are then
  ''' written with the attributes the provider gives.
  ''' </summary>
  <ObjectAttributeProvider(GetType(IP2DaliControlGearDiscoveryRequestParametersJsonAttributeProvider))>
  Public Class IP2DaliControlGearDiscoveryRequestParametersJsonWriter
    Inherits ComponentJsonWriter

#Region "Properties"

    ''' <summary>
    ''' Typed view over the base ObjectToWrite. The getter casts, so it expects a parameters
    ''' instance to have been set.
    ''' </summary>
    Public Overloads Property ObjectToWrite As IP2DaliControlGearDiscoveryRequestParameters
      Get
        Return CType(MyBase.ObjectToWrite, IP2DaliControlGearDiscoveryRequestParameters)
      End Get
      Set(value As IP2DaliControlGearDiscoveryRequestParameters)
        MyBase.ObjectToWrite = value
      End Set
    End Property

#End Region

#Region "IObjectJsonWriter"

    ''' <summary>
    ''' Accepts the parameters class and any subclass of it.
    ''' </summary>
    Public Overloads Overrides Function CanWrite(objectType As Type) As Boolean
      Return GetType(IP2DaliControlGearDiscoveryRequestParameters).IsAssignableFrom(objectType)
    End Function

#End Region

  End Class

#End Region

End Namespace
