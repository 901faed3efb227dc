' A serializable component holding one named preset, made of the full name of the resource type it
' applies to and that resource's XML data. Both values are string properties kept in the inherited
' Properties collection and found there by name.
Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Configuration
  ''' <summary>
  ''' A named preset of a resource configuration: the XML of the resource (ObjectXmlHelper) and the
  ''' full name of the resource type it applies to.
  ''' </summary>
  <Serializable>
  Public Class PreConfiguration
    Inherits Braretix.Shared.Properties.Component

    Public ReadOnly Property ConfigurationType() As GenericProperty(Of String)
      Get
        Return DirectCast(Properties("ConfigurationType"), GenericProperty(Of String))
      End Get
    End Property

    Public ReadOnly Property ConfigurationData() As GenericProperty(Of String)
      Get
        Return DirectCast(Properties("ConfigurationData"), GenericProperty(Of String))
      End Get
    End Property

    ''' <summary>
    ''' Used by callers that fill the preset later; its name is the empty string.
    ''' </summary>
    Public Sub New()
      MyBase.New(String.Empty)
    End Sub

    Public Sub New(ByVal name As String, ByVal configurationType As String, ByVal configurationData As String)
      MyBase.New(name)
      Me.ConfigurationType.Value = configurationType
      Me.ConfigurationData.Value = configurationData
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      ' These names must match the lookups made by ConfigurationType and ConfigurationData, since
      ' both getters index Properties with the same strings.
      AddProperty(New GenericProperty(Of String)(Me, "ConfigurationType"))
      AddProperty(New GenericProperty(Of String)(Me, "ConfigurationData"))

      Save()
    End Sub

  End Class
End Namespace
