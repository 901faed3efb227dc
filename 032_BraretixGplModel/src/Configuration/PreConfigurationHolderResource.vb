Imports System.Runtime.Serialization
Imports Braretix.Shared.Properties

Namespace Configuration
  ''' <summary>
  ''' Holds the resource configuration presets of the project (exported and imported by the
  ''' pre-configuration forms). The platform's device template gives how many holders there are.
  ''' </summary>
  <Serializable>
  <DefaultResourceMode(ResourceMode.InactiveAllowed)>
  <PlatformResource(GetType(Platforms.Platform))>
  Public Class PreConfigurationHolderResource
    Inherits AdvancedConfigurableResource

    Public ReadOnly Property PreConfigurations() As GenericProperty(Of ObjectPropertyContainerCollection(Of PreConfiguration))
      Get
        Return DirectCast(Properties("PreConfigurations"), GenericProperty(Of ObjectPropertyContainerCollection(Of PreConfiguration)))
      End Get
    End Property

    Public Sub New(ByVal index As Integer)
      MyBase.New(index)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
      MyBase.InitializeProperties()

      Properties.Add(New GenericProperty(Of ObjectPropertyContainerCollection(Of PreConfiguration))(Me, "PreConfigurations", New ObjectPropertyContainerCollection(Of PreConfiguration)))
    End Sub

  End Class
End Namespace
