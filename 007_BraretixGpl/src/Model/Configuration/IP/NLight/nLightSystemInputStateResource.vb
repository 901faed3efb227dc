' Pole-scoped nLight resource for the SystemInState feature, exposed as a BACnet binary input.
' Pole handling and the short name come from NLightDevicePoleBacnetObjectResource, which formats
' them from the Feature returned here.
Imports System
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Gpl.Model.Configuration.IP.NLight
Imports Braretix.Gpl.Model.Shapes.Blocks.IP.NLight
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Shared.Collections
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.NLight
   <Serializable()>
   <System.ComponentModel.Description("nLight System Input State")>
   <DefaultResourceMode(ResourceMode.Discrete + ResourceMode.Sensor + ResourceMode.Network)>
   <ResourceConfigurationInfoAttribute("NLightSystemInputState")>
   <ResourceBlockInfo(GetType(NLightDevice))>
   Public Class NLightSystemInputStateResource
      Inherits NLightDevicePoleBacnetObjectResource


      Public Overrides ReadOnly Property Feature As NLightFeature
         Get
            ' The short name is built from this feature's attributes; if the feature is not marked
            ' pole-applicable, ShortFormatPoleFeature returns an empty name.
            Return NLightFeature.SystemInState
         End Get
      End Property

      Public Overrides ReadOnly Property ObjectType As ObjectType
         Get
            Return ObjectType.BinaryInput
         End Get
      End Property

      Public Sub New(index As Integer)
         MyBase.New(index)
      End Sub

      Protected Sub New(info As SerializationInfo, context As StreamingContext)
         MyBase.New(info, context)
      End Sub

   End Class
End Namespace
